' Runs an update over a set of links through the injected updater, passing the current
' ignore-outdated option, then reports usage statistics. A running flag blocks re-entry, so a call
' made while an update is in progress returns at once without updating or tracking. Once an update
' starts, it records how many results had an unsupported story type and a summary of the link
' count, the option and the view. Whether or not the update succeeds, it then forces a garbage
' collection and clears the flag.
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Updater
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.ExcelLinkManager
    Public Class UpdateLinksCommand
        Implements IUpdateLinksCommand

        Private ReadOnly _ignoreOutdatedDataIssuesOption As IgnoreOutdatedDataIssuesOption
        Private _updateIsRunning As Boolean
        Private ReadOnly _linksUpdater As ILinksUpdater

        Public Sub New(ignoreOutdatedDataIssuesOption As IgnoreOutdatedDataIssuesOption,
                       linksUpdater As ILinksUpdater)
            _ignoreOutdatedDataIssuesOption = ignoreOutdatedDataIssuesOption
            _linksUpdater = linksUpdater
        End Sub

        Public Sub Execute(linksToUpdate As IEnumerable(Of ILorviLinLink), viewType As ViewType) Implements IUpdateLinksCommand.Execute
            If _updateIsRunning Then
                Return
            End If

            _updateIsRunning = True

            Try
                ' Links that do not derive from LorviLinLinkBase are skipped without notice and
                ' not counted below.
                Dim links As List(Of LorviLinLinkBase) = linksToUpdate.OfType(Of LorviLinLinkBase)().ToList()

                Dim updateResults As List(Of UpdateResultDetail) = _linksUpdater.Update(links, _ignoreOutdatedDataIssuesOption.Value)

                Dim unsupportedStoryTypesCount = updateResults.AsEnumerable().Count(Function(ByVal result As UpdateResultDetail) result.Result = UpdateResult.UnsupportedStoryType)
                StatsTracker.TrackRepeatedActions(LorviLinActions.InfoNoAccessToDestinationStory, unsupportedStoryTypesCount, Nothing)

                ' A viewType of 0 reports "Slides" and any other value reports "Sources"; the
                ' interpolated string keeps its line breaks and leading spaces.
                Dim data As New SingleMetadata($"Links: {links.Count},
                                                    Ignore outdated: {If(_ignoreOutdatedDataIssuesOption.Value, "On", "Off")}
                                                    From: {If(viewType = 0, "Slides", "Sources")}")
                StatsTracker.TrackSingleAction(LorviLinActions.PPTUpdateXLLinkManagerUpdate, data)
            Finally
                GarbageCollection.GarbageCollect()
                _updateIsRunning = False
            End Try
        End Sub
    End Class

End Namespace
