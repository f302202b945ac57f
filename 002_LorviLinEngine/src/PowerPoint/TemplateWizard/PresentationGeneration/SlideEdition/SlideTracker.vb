' Collects what was inserted during a generation run and reports it afterwards as stats.
' AddSlideFromLibrary and AddSlideClone append text descriptions and keep a running clone count.
' SendTracks then sends one repeated-action track per non-empty group. SendTracks does not clear
' the lists, so calling it twice reports the same data again.
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition

    Public Class SlideTracker

        Private ReadOnly _insertedSlidesFromLibrary As List(Of String)
        Private ReadOnly _insertedSlideClones As List(Of String)
        ''' <summary>
        ''' Counts individual clones across all groups, not the number of groups.
        ''' </summary>
        Private _slideClonesTotalNumber As Integer

        Sub New()
            _insertedSlidesFromLibrary = New List(Of String)
            _insertedSlideClones = New List(Of String)
            _slideClonesTotalNumber = 0
        End Sub

        Public Sub AddSlideFromLibrary(slidePartId As String, slideDeck As ICache(Of IStoredSlideDeck))
            _insertedSlidesFromLibrary.Add($"{slidePartId}: {slideDeck.GetStoredItemMetadata()}")
        End Sub

        Public Sub AddSlideClone(slideClones As SlideClones)
            ' Each clone is named by the value of its first text part in dictionary order. First
            ' throws if a clone has no text parts.
            Dim insertedSlideCloneNames As List(Of String) = slideClones.Clones.
                Select(Function(clone) clone.TextParts.First.Value).ToList()
            ' For example, part "Team" with clones named "A" and "B" records "Team (2 clones):
            ' A|B" and adds 2 to the total. An empty clone list records nothing.
            If insertedSlideCloneNames.Any() Then
                _insertedSlideClones.Add($"{slideClones.SlidePartId} ({insertedSlideCloneNames.Count} clones): " &
                                         $"{String.Join("|", insertedSlideCloneNames)}")
                _slideClonesTotalNumber += insertedSlideCloneNames.Count
            End If
        End Sub

        Public Sub SendTracks()
            ' The clone track uses the clone total as its count, while the library track uses the
            ' number of entries.
            If (_slideClonesTotalNumber > 0) Then
                Dim templateWizardMetadata = New TemplateWizardMetadata(_insertedSlideClones)
                StatsTracker.TrackRepeatedActions(LorviLinActions.PPTTemplateWizardSlideClones, _slideClonesTotalNumber,
                                                  templateWizardMetadata)
            End If

            If _insertedSlidesFromLibrary.Any Then
                Dim templateWizardMetadata = New TemplateWizardMetadata(_insertedSlidesFromLibrary)
                StatsTracker.TrackRepeatedActions(LorviLinActions.PPTTemplateWizardSlidesFromLibrary,
                                                  _insertedSlidesFromLibrary.Count,
                                                  templateWizardMetadata)
            End If
        End Sub

    End Class
End Namespace
