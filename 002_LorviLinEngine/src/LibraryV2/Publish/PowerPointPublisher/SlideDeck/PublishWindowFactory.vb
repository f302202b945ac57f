' Builds the publish and replace windows for a slide selection, including their view models. Both
' windows share GetPreviewableSlideInformations. That method orders the slides, gets their
' thumbnails and works out each slide's lock flags. Library slides take their lock state from
' their source slide, which is found through the injected SourceSlideHelper. The publish window
' also wires a uniqueness check on the new name against the other names in the destination folder.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading.Tasks
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language.Messages.LibraryV2.Publish
Imports LorviLin.Engine.LibraryV2.Common.Tags
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck.UI
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend Class PublishWindowFactory

        Private ReadOnly _thumbnailProvider As IThumbnailProvider
        Private ReadOnly _sourceSlideHelper As SourceSlideHelper

        Public Sub New(thumbnailProvider As IThumbnailProvider, sourceSlideHelper As SourceSlideHelper)
            _thumbnailProvider = thumbnailProvider
            _sourceSlideHelper = sourceSlideHelper
        End Sub

        Public Function GetPublishWindow(destination As String,
                                         renamedStorageUnitName As String,
                                         selection As SlideRange,
                                         parametersForPublishViewModel As ParametersForPublishViewModel,
                                         otherCollectionsInFolderNames As List(Of String),
                                         renameStorageUnitFunc As Func(Of String, Task)) As PublishSlidesWindow
            ' The preview list is built first because the window view model needs it at
            ' construction.
            Dim slideInformationViewModels As List(Of PreviewableSlideInformationViewModel) = GetPreviewableSlideInformations(selection)


            Dim title = String.Format(PublishWindow.PublishSlidesIn, destination)
            Dim contentParentInformationViewModel As New ContentParentInformationViewModel(title, otherCollectionsInFolderNames)

            ' The only rule on the name field is uniqueness against
            ' CurrentStorageUnitNamesInFolder, which comes from otherCollectionsInFolderNames. A
            ' name already in that list shows the NameAlreadyExists message.
            Dim validations = New TextValidationRuleSet(New IValidationRule() {
                New ItemIsUnique(contentParentInformationViewModel.CurrentStorageUnitNamesInFolder, PublishWindow.NameAlreadyExists)
            })

            Dim singleDataValidation = New SingleDataValidation(validations)

            ' The field starts with renamedStorageUnitName, so the suggested name is validated
            ' against the same rule as any typed name.
            Dim textBoxViewModel = New TextBoxViewModel(singleDataValidation) With {
                .Text = renamedStorageUnitName
            }
            Dim fieldWithWarningViewModel = New FieldWithWarningViewModel(textBoxViewModel)

            Dim publishSlideDeckWindowViewModel As New PublishSlidesWindowViewModel(destination, slideInformationViewModels,
                                                                                    parametersForPublishViewModel, contentParentInformationViewModel,
                                                                                    fieldWithWarningViewModel, renameStorageUnitFunc)
            Return New PublishSlidesWindow(publishSlideDeckWindowViewModel)
        End Function

        Private Function GetPreviewableSlideInformations(selection As SlideRange) As List(Of PreviewableSlideInformationViewModel)

            ' Sorting by SlideIndex gives a stable order. The thumbnails are made from this same
            ' sorted list, so thumbnails(index) below pairs each slide with its own picture,
            ' provided CreateThumbnails returns one entry per slide in order.
            Dim orderedSlides = selection.ToList().OrderBy(Function(s) s.SlideIndex).ToList()
            Dim thumbnails As List(Of Byte()) = _thumbnailProvider.CreateThumbnails(orderedSlides)

            Return orderedSlides.Select(Function(s, index)
                                            Dim isFromLibrary = s.IsIndividualSlideFromLibrary()
                                            Dim isSourceLocked = IsSlideSourceLocked(s)
                                            ' The lock flag shown for a library slide is its
                                            ' source slide's state; for any other slide it is the
                                            ' slide's own state. Example: a library slide whose
                                            ' source is locked shows as locked even if the slide
                                            ' itself is not.
                                            Return New PreviewableSlideInformationViewModel(thumbnails(index),
                                                                                            _thumbnailProvider.GetSourceThumbnailOrNothing(s),
                                                                                            If(isFromLibrary, isSourceLocked, s.IsLocked()),
                                                                                            isFromLibrary, IsSlideLockable(s), isSourceLocked)
                                        End Function).
                ToList()
        End Function

        Private Function IsSlideSourceLocked(slide As Slide) As Boolean

            ' Only individual library slides have a source to check; every other slide counts as
            ' not source-locked.
            If Not slide.IsIndividualSlideFromLibrary() Then
                Return False
            End If

            Dim sourceSlide = _sourceSlideHelper.GetSourceSlideOrNothing(slide)

            ' A library slide whose source cannot be found is treated as unlocked rather than
            ' failing.
            If sourceSlide Is Nothing Then
                Return False
            End If

            Return sourceSlide.IsLocked
        End Function

        Private Shared Function IsSlideLockable(slide As Slide) As Boolean
            ' Agenda slides, section and subsection dividers, and the presentation's title slide
            ' cannot be locked.
            Return Not slide.IsAgendaSlideOrSectionOrSubsectionDivider() AndAlso Not IsTitleSlide(slide)
        End Function

        Private Shared Function IsTitleSlide(slide As Slide) As Boolean
            Dim titleSlide = slide.TryGetParentPresentation()?.GetTitleSlide

            ' Slides are compared by SlideID rather than by position, so a moved title slide is
            ' still recognised. A slide without a parent presentation or title slide yields False.
            Return titleSlide IsNot Nothing AndAlso titleSlide.SlideID = slide.SlideID
        End Function

        Public Function GetReplaceWindow(cachedSlideDeck As ICache(Of IStoredSlideDeck), selection As SlideRange, parametersForReplaceViewModel As ParametersForReplaceViewModel) As ReplaceSlidesWindow
            ' The title names the stored deck being replaced, not a destination folder.
            Dim nameOfOriginalSlideDeck = cachedSlideDeck.StoredItem.Name
            Dim slideInformationViewModels As List(Of PreviewableSlideInformationViewModel) = GetPreviewableSlideInformations(selection)

            Dim slidesToReplacePreview = New PreviewableSlideDeckViewModel(slideInformationViewModels)
            ' The preview is adjusted to the replace parameters before the window view model is
            ' built from it.
            slidesToReplacePreview.AdaptToUpdatedParameters(parametersForReplaceViewModel)

            Dim title = String.Format(PublishWindow.ReplaceSlidesIn, nameOfOriginalSlideDeck)

            ' An empty name list is passed because replacing keeps the existing deck rather than
            ' creating a new name.
            Dim contentParentInformationViewModel As New ContentParentInformationViewModel(title, New List(Of String))

            Dim replaceSlideDeckWindowViewModel As New ReplaceSlidesWindowViewModel(slidesToReplacePreview,
                                                                                    parametersForReplaceViewModel,
                                                                                    contentParentInformationViewModel,
                                                                                    cachedSlideDeck)
            Return New ReplaceSlidesWindow(replaceSlideDeckWindowViewModel)
        End Function
    End Class
End Namespace
