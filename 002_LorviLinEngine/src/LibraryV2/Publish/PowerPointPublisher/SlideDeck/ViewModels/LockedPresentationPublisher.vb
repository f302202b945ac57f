' Publishes a locked copy of the selected slides instead of the live presentation. The first time
' it is needed, the selected slides are written in locked state to a temporary file whose name
' comes from the presentation name. The override check and the publish step both open that same
' file and delegate to a publisher that the injected factory builds over all of its slides. The
' storage unit name and the outdated-notification flag are copied into each delegate when it is
' built, so they must be set before either call.
Imports System.IO
Imports System.Threading.Tasks
Imports Microsoft.Office.Core
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Helpers
Imports LorviLin.Engine.LibraryV2.Helpers.Conventions
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

    Friend Class LockedPresentationPublisher
        Implements IPublisherWithParameters

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange
        Private ReadOnly _slidePublisherFactory As SlidePublisherFactory
        ''' <summary>
        ''' Lazy so the locked copy is produced at most once per instance, on the first call that
        ''' needs it, and then shared by the override check and the publish step.
        ''' </summary>
        Private ReadOnly _lockedFile As Lazy(Of FileInfo)

        Private ReadOnly Property LockedFile As FileInfo
            Get
                Return _lockedFile.Value
            End Get
        End Property

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, application As Microsoft.Office.Interop.PowerPoint.Application,
                       slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange, slidePublisherFactory As SlidePublisherFactory)

            _presentation = presentation
            _application = application
            _slideRange = slideRange
            _slidePublisherFactory = slidePublisherFactory
            _lockedFile = New Lazy(Of FileInfo)(Function() GetLockedTempFile())
        End Sub

        Private Function GetLockedPublisher(lockedPresentation As Microsoft.Office.Interop.PowerPoint.Presentation, slideRangeToPublish As Microsoft.Office.Interop.PowerPoint.SlideRange) As IPublisherWithParameters
            ' A new delegate is built on every call and sees only the locked presentation, so the
            ' current settings are pushed into it here each time.
            Dim publisher As IPublisherWithParameters = _slidePublisherFactory.GetPublisher(lockedPresentation, slideRangeToPublish)
            publisher.SetStorageUnitName(_storageUnitName)
            publisher.NotifyWhenOutdated = NotifyWhenOutdated
            Return publisher
        End Function

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisherWithParameters.IsOverrideUnNecessaryOrAuthorizedByUser
            Dim check As Boolean
            Dim publisherHelper As New PresentationHelper(_application)
            ' The result is captured inside the callback, so the caller gets the delegate's answer
            ' for the locked copy rather than for the live slides.
            publisherHelper.WithOpenedPresentation(LockedFile.FullName, Sub(lockedPres)
                                                                            Dim publisher As IPublisherWithParameters = GetLockedPublisher(lockedPres, lockedPres.Slides.Range())
                                                                            check = publisher.IsOverrideUnNecessaryOrAuthorizedByUser()
                                                                        End Sub)
            Return check
        End Function

        Private _storageUnitName As String
        Public Sub SetStorageUnitName(name As String) Implements IPublisherWithParameters.SetStorageUnitName
            _storageUnitName = name
        End Sub

        Private Function GetLockedTempFile() As FileInfo
            Dim slideLocker As New SlideLocker
            Dim lockedTempFileInfo As FileInfo = FileSystem.ForceCreateNewTempFileWithName(_presentation.Name, 0)
            ' The file is removed right after creation so that only its path is kept; the locker
            ' below writes the locked slides to that path.
            lockedTempFileInfo.TrySaferDelete()
            ' Only the slides in _slideRange are written, in locked state, with the live
            ' presentation as their source.
            slideLocker.SetLockedSlidesState(_presentation, _slideRange, lockedTempFileInfo.ToStructuredPath.PathAsString, True)
            Return lockedTempFileInfo
        End Function

        Public Async Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisherWithParameters.PublishAsync
            ' Opened not read-only, not untitled and with no window, so the copy stays out of the
            ' user's view while it is published.
            Dim lockedPres As Microsoft.Office.Interop.PowerPoint.Presentation = Engine.PowerPoint.Application.Presentations.Open(LockedFile.ToStructuredPath.PathAsString, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriStateExtensions.ToMsoTriState(False))
            Dim slideRangeToPublish As Microsoft.Office.Interop.PowerPoint.SlideRange = lockedPres.Slides.Range()
            Dim publisher As IPublisherWithParameters = GetLockedPublisher(lockedPres, slideRangeToPublish)
            Dim distantStorageUnit As IDistantStorageUnit = Await publisher.PublishAsync()
            ' Statistics count dynamic library items on the original selection, not on the locked
            ' copy.
            SlidesDynamicLibraryItemsHelper.SendStatsCountingDynamicLibraryItems(_slideRange.ToList, LorviLinActions.Library_StoreSlide_AsDeck)
            ' Closed without saving once the upload has finished, so the file on disk stays as the
            ' locker wrote it.
            lockedPres.CloseWithoutSaving()
            Return distantStorageUnit
        End Function

        Public Property NotifyWhenOutdated As Boolean = False Implements IPublisherWithParameters.NotifyWhenOutdated
    End Class

End Namespace
