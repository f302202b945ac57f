' Holds the shared behaviour of a link between exported content and its Excel source, and runs
' batch updates of many links. UpdateHideCommentsAndDeactivate nests its scopes: Excel
' deactivation, hidden comments, collected candidate sources, disabled autosave and, for batches
' of more than one, a flag set on each Excel add-in. Inside, each link calls UpdateSingleImport
' with the source list at its own index, and each result goes into resList, which
' LinkUpdatesNotifier receives at the end. Using and Finally undo every scope in reverse order,
' including on cancellation, which is checked between stages.
Imports Ninject
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Updater
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.LorviLinLink
    ''' <summary>
    ''' Subclasses supply the destination-specific work (selecting, replacing data, page, file,
    ''' autosave, removal). The base class decides whether an update may happen at all.
    ''' </summary>
    Public MustInherit Class LorviLinLinkBase
        Implements ILorviLinLink

        Public Property ExportedData As IExportedData Implements ILorviLinLink.ExportedData
        Public Property StoredSourceInformation As LinkStoredInformation Implements ILorviLinLink.StoredSourceInformation
        Public Property DestinationApplication As ExportDestination Implements ILorviLinLink.DestinationApplication

        ''' <summary>
        ''' Checked only for Nothing before UpdateDataFromObject. When set, it is passed to the
        ''' preferred source's chart data update.
        ''' </summary>
        Protected Property ExportLastDestination As IExportLastDestination

        Public MustOverride Function SelectLinkInPresentation(onError As Action) As Boolean Implements ILorviLinLink.SelectLinkInPresentation
        Public MustOverride Sub UpdateDataFromObject(source As IImportSource) Implements ILorviLinLink.UpdateDataFromObject
        Public MustOverride ReadOnly Property PageNumber As String Implements ILorviLinLink.PageNumber
        Public MustOverride ReadOnly Property FileName As String Implements ILorviLinLink.FileName
        Public MustOverride Sub DestroyLink() Implements ILorviLinLink.DestroyLink
        Public MustOverride Property DestinationHasAutoSaveOn() As Boolean

        Public Overridable ReadOnly Property Name As String Implements ILorviLinLink.Name
            Get
                Return StoredSourceInformation.SourceName
            End Get
        End Property

        ''' <summary>
        ''' Releases the exported data and clears the reference, so a second call does nothing.
        ''' </summary>
        Public Overridable Sub Release() Implements ILorviLinLink.Release
            If ExportedData IsNot Nothing Then
                ExportedData.Release()
                ExportedData = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Runs a fixed order of gates and stops at the first one that fails: conflict or
        ''' state-only mode, source availability, destination readiness, then Word story type.
        ''' UpdateDataFromObject runs only when all of them pass. makeSheetsVisible is passed by
        ''' reference, so a value set by GetAvailability for one link is seen by the later links in
        ''' the batch loop.
        ''' </summary>
        Public Function UpdateSingleImport(potentialSources As List(Of IImportSource), ignoreDateConflicts As Boolean, onlyUpdateState As Boolean, showMsgBoxIfAuthorLockedInWord As Boolean, ByRef makeSheetsVisible? As Boolean) As ImportExcel.UpdateAll.UpdateResultDetail Implements ILorviLinLink.UpdateSingleImport
            Log.Info($"Looking for potential conflicts in {potentialSources.Count.ToString} sources")
            Dim conflictStateFinder = New ConflictStateFinder(potentialSources, Me)
            Dim conflictState = conflictStateFinder.ComputeState
            Dim preferredSource = conflictState.PreferredSource
            ' Duplicates are unrecorded before any early return. They are therefore removed even
            ' when onlyUpdateState is set or a conflict stops the update.
            UnrecordDuplicates(conflictState)
            ' Only the result code is reset here; HasConflict is read separately below.
            If ignoreDateConflicts AndAlso conflictState.UpdateResult = UpdateResult.DateConflict Then
                Log.Info("Date conflict detected but ignoring date conflicts")
                conflictState.UpdateResult = UpdateResult.Ok
            End If
            Dim lastExportDate = ExportID.GetTimeFromString(StoredSourceInformation.Id.StrLastExportDate)
            ' The result is built before the gates. Every early return therefore still reports the
            ' result code, the preferred source and the source list compared against the stored
            ' last export date.
            Dim updateResultDetail = New ImportExcel.UpdateAll.UpdateResultDetail(conflictState.UpdateResult, preferredSource?.Wb, preferredSource?.SheetName, ImportExcel.UpdateAll.SourceInfo.Create(potentialSources, lastExportDate), ExportedData.ID) With {
                .UpdatedLink = Me
            }
            If onlyUpdateState OrElse conflictState.HasConflict Then
                Log.Info($"Do not update because: OnlyUpdateState:{onlyUpdateState.ToString}; HasConflict:{conflictState.HasConflict.ToString}")
                Return updateResultDetail
            End If
            ' Reached only when there is no conflict and the call is not state-only; from here on
            ' preferredSource is used directly.
            updateResultDetail.SourceAvailability = preferredSource.GetAvailability(makeSheetsVisible)
            If Not updateResultDetail.SourceAvailability.IsOk Then
                Log.Info($"Do not update because source is not ready for update: {updateResultDetail.SourceAvailability.UserFriendlyText}")
                Return updateResultDetail
            End If
            ' A failed readiness check is reported as AuthorLockingInWord, whatever the
            ' destination type.
            If Not IsDestAppReady(showMsgBoxIfAuthorLockedInWord) Then
                Log.Info("Do not update because destination application is not ready: Set UpDateResult to AuthorLocking")
                updateResultDetail.Result = UpdateResult.AuthorLockingInWord
                Return updateResultDetail
            End If
            Dim exportedFieldWord = TryCast(ExportedData, ExportedWordInlineShape)
            If exportedFieldWord IsNot Nothing AndAlso Not exportedFieldWord.StoryTypeIsSupported Then
                Log.Info("Do not update because the exported object is located in an unsupported story type")
                updateResultDetail.Result = UpdateResult.UnsupportedStoryType
                Return updateResultDetail
            End If
            Log.Info("calling UpdateDataFromObject")
            If ExportLastDestination IsNot Nothing Then
                preferredSource.SourceInfo.UpdateChartAdditionalData(ExportLastDestination)
            End If
            UpdateDataFromObject(preferredSource)
            updateResultDetail.Result = UpdateResult.Ok
            ' After the update, the result refers to a link rebuilt from ExportedData instead of
            ' Me.
            updateResultDetail.UpdatedLink = ExportedData.ToLorviLinLink
            Return updateResultDetail
        End Function

        Private Shared Sub UnrecordDuplicates(conflictState As ConflictState)
            UnrecordDuplicatesAndUpdateSources(conflictState, Nothing)
        End Sub

        ''' <summary>
        ''' Each duplicate is unrecorded by the add-in of that duplicate's own Excel application.
        ''' When sources is given, the duplicate is also removed from that list; UnrecordDuplicates
        ''' passes Nothing to skip this step.
        ''' </summary>
        Public Shared Sub UnrecordDuplicatesAndUpdateSources(conflictState As ConflictState, sources As List(Of IImportSource))
            If conflictState.HasDuplicatesToUnrecord Then
                Log.Info($"Removing {conflictState.DuplicatesToUnrecord.Count.ToString} duplicates")
                For Each duplicateSource In conflictState.DuplicatesToUnrecord
                    Dim excelAddinWrapper = (New AddinFinder).GetExcelAddinWrapper(duplicateSource.Application)
                    excelAddinWrapper.ExposedUnrecordExport(duplicateSource)
                    sources?.Remove(duplicateSource)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The base class treats the destination as always ready; the Word text link overrides this
        ''' with an author-lock check.
        ''' </summary>
        Public Overridable Function IsDestAppReady(showMsgBoxIfAuthorLockedInWord As Boolean) As Boolean Implements ILorviLinLink.IsDestAppReady
            Return True
        End Function

        ''' <summary>
        ''' Entry point of a batch update. If cancellation arrives right after deactivation, the
        ''' method returns before the notifier runs. If it arrives later, the inner calls return
        ''' normally and the notifier still receives the partial resList.
        ''' </summary>
        Friend Shared Sub UpdateHideCommentsAndDeactivate(excelInstances As List(Of Microsoft.Office.Interop.Excel.Application), links As List(Of LorviLinLinkBase), resList As ObjectModel.ObservableCollection(Of LorviLin.Engine.ImportExcel.UpdateAll.UpdateResultDetail),
                                              onlyUpdateState As Boolean, ignoreDateConflicts As Boolean, cancellationToken As Threading.CancellationToken)
            Log.Info($"{NameOf(UpdateHideCommentsAndDeactivate)} Start")

            ' Deactivation lasts for the whole update and is undone when the Using block ends.
            Using excelDeactivator = New ExcelDeactivator(excelInstances)
                excelDeactivator.Execute()
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If
                UpdateAndHideComments(excelInstances, links, resList, onlyUpdateState, ignoreDateConflicts, cancellationToken)
            End Using

            Tools.NinjectHelpers.NinjectKernel.Get(Of LinkUpdatesNotifier)().ProcessUpdateResultDetails(resList.ToList)

        End Sub

        Private Shared Sub UpdateAndHideComments(excelInstances As List(Of Microsoft.Office.Interop.Excel.Application), links As List(Of LorviLinLinkBase), resList As ObjectModel.ObservableCollection(Of LorviLin.Engine.ImportExcel.UpdateAll.UpdateResultDetail),
                                                  onlyUpdateState As Boolean, ignoreDateConflicts As Boolean, cancellationToken As Threading.CancellationToken)
            ' This setting controls how CommentsVisibilitySwitcher restores comments. Restore in
            ' the Finally block runs even on cancellation or an exception.
            Dim restoreCommentsVisibility = EffectiveSettings.Instance.ExportRestoreCommentsVisibility
            Using commentsSwitcher = New Tools.Excel.CommentsVisibilitySwitcher(restoreCommentsVisibility)
                Try
                    commentsSwitcher.Hide(excelInstances)
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If
                    UpdateMultipleLinks(excelInstances, links, resList, onlyUpdateState, ignoreDateConflicts, cancellationToken)
                Finally
                    commentsSwitcher.Restore(excelInstances)
                End Try
            End Using
        End Sub

        Private Shared Sub UpdateMultipleLinks(excelInstances As List(Of Microsoft.Office.Interop.Excel.Application), links As List(Of LorviLinLinkBase), resList As ObjectModel.ObservableCollection(Of LorviLin.Engine.ImportExcel.UpdateAll.UpdateResultDetail),
                                               onlyUpdateState As Boolean, ignoreDateConflicts As Boolean, cancellationToken As Threading.CancellationToken)
            ' Starts as an empty list so the Finally disposal loop still works if collecting
            ' sources throws.
            Dim potentialSources As New List(Of List(Of IImportSource))
            Try
                ' Returns one list of candidate sources per link, matched to the links by index.
                potentialSources = WorkbookParser.GetPotentialSourcesMultiple(excelInstances, links)
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If
                UpdateMultipleLinks(potentialSources, excelInstances, links, resList, onlyUpdateState, ignoreDateConflicts, cancellationToken)
            Finally
                ' Disposes every candidate source of every link once the update ends, whether it
                ' succeeded, was cancelled or failed.
                For counterLink = 0 To potentialSources.Count - 1
                    For Each setents In potentialSources(counterLink)
                        setents.Dispose()
                    Next
                Next
            End Try
        End Sub

        Private Shared Sub UpdateMultipleLinks(potentialSources As List(Of List(Of IImportSource)), excelInstances As List(Of Microsoft.Office.Interop.Excel.Application), links As List(Of LorviLinLinkBase), resList As ObjectModel.ObservableCollection(Of LorviLin.Engine.ImportExcel.UpdateAll.UpdateResultDetail),
                                               onlyUpdateState As Boolean, ignoreDateConflicts As Boolean, cancellationToken As Threading.CancellationToken)
            ' Autosave stays disabled for the whole loop, and the Using block restores it.
            Using autoSaveDisabler = New AutoSaveDisabler(links, potentialSources, onlyUpdateState)
                autoSaveDisabler.Disable()
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If
                Dim addinFinder As New AddinFinder
                Try
                    ' The number of updates is the count of per-link source lists, so a
                    ' single-link update never sets the flag.
                    SetExportUpdateOngoing(excelInstances, addinFinder, potentialSources.Count, True)
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If

                    Log.Info("Start multiple update loop")

                    Dim makeSheetsVisible As Boolean? = Nothing
                    For counterLink = 0 To links.Count - 1
                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If
                        ' Only the first link passes True for showing the author-lock message box;
                        ' every later link passes False.
                        Dim updateResultDetail = links(counterLink).UpdateSingleImport(potentialSources(counterLink), ignoreDateConflicts, onlyUpdateState, counterLink = 0, makeSheetsVisible)
                        resList.Add(updateResultDetail)
                    Next

                    Log.Info("End multiple update loop")

                Finally
                    ' Runs even after a Return inside the Try, so the flag set before the loop is
                    ' cleared.
                    SetExportUpdateOngoing(excelInstances, addinFinder, potentialSources.Count, False)
                End Try

            End Using
        End Sub

        Private Shared Sub SetExportUpdateOngoing(excelInstances As List(Of Microsoft.Office.Interop.Excel.Application), addinFinder As AddinFinder, numberOfUpdates As Integer, start As Boolean)
            ' Needs both more than one update and the ExportUndoAutocolor setting; otherwise
            ' nothing is sent to the add-ins.
            If numberOfUpdates > 1 AndAlso EffectiveSettings.Instance.ExportUndoAutocolor Then
                ' Also set export update ongoing push color
                For Each excelApp In excelInstances
                    Dim excelAddinWrapper = addinFinder.GetExcelAddinWrapper(excelApp)
                    excelAddinWrapper.SetExportUpdateOngoing(start)
                Next
            End If
        End Sub

        ''' <summary>
        ''' True when the range lies inside a tracked deletion. A range with no revisions returns
        ''' False at once, and revisions of other types are skipped.
        ''' </summary>
        Protected Shared Function IsPartOfRevisionsAndHasBeenDeleted(range As Microsoft.Office.Interop.Word.Range) As Boolean
            Dim revisions = range.Revisions
            If revisions.Count = 0 Then
                Return False
            End If
            For Each revision As Microsoft.Office.Interop.Word.Revision In revisions
                If revision.Type = Microsoft.Office.Interop.Word.WdRevisionType.wdRevisionDelete Then
                    If range.InRange(revision.Range) Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
