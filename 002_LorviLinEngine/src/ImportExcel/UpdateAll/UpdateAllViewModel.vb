' Backs the Update All window. It groups the exported data links of the active document, or of
' every open document, by destination file name into DestinationFileViewModel items. From there
' the user can select links, refresh their state, update them from Excel, open their source
' workbooks or remove every link. Updates run synchronously through TryToUpdateList, which locks
' the view, checks a cancellation token between steps and fills a result collection. Each Add
' notification on that collection refreshes the LinkViewModel at the same position. Section
' numbers are computed on a background task, which is cancelled and restarted whenever the
' document scope changes.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelExport.UpdateAll.ExcelLinkManagerService
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Dialogs
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.UpdateAll
Public Class UpdateAllViewModel
    Inherits NotifyPropertyChangedBase

    ''' <summary>
    ''' Raised once per result added during an update, with the link view model's Index and the
    ''' destination file that holds it.
    ''' </summary>
    Public Event LinkUpdated As Action(Of Integer, DestinationFileViewModel)

    Private ReadOnly _excelLinkManagerService As IExcelLinkManagerService
    Private ReadOnly _applicationWrapper As IOfficeApplicationWrapper
    ''' <summary>
    ''' Cached value: the getter recomputes it from the files on every read, so the setter's
    ''' equality check compares against the last value read or set.
    ''' </summary>
    Private _selectAll As Boolean
    Private _ignoreOutDatedWarnings As Boolean
    Private _includeAllOpenDocuments As Boolean
    Private _locked As Boolean
    Private _selectionMessage As String
    ''' <summary>
    ''' Results are added in the same order as the selected links, and each result's position is
    ''' used to find its LinkViewModel.
    ''' </summary>
    Private _updateResult As ObservableCollection(Of UpdateResultDetail)
    ''' <summary>
    ''' Non-Nothing only while LaunchUpdates runs; UpdateOngoing and CancelUpdate both depend on
    ''' that.
    ''' </summary>
    Private _updateCancellationTokenSource As CancellationTokenSource
    ''' <summary>
    ''' Replaced by each StartSettingSectionNumbers call and Nothing until the first one.
    ''' </summary>
    Private _sectionNumbersCancellationTokenSource As CancellationTokenSource
    Private ReadOnly _modalWindowDisplayer As IModalWindowDisplayer

    Public Property TextExportsWereHidden As Boolean
    Public Property ShouldBeClosed As Boolean
        Get
            Return _shouldBeClosed
        End Get
        Set(ByVal value As Boolean)
            _shouldBeClosed = value
            NotifyPropertyChanged("ShouldBeClosed")
        End Set
    End Property

    Public Property SelectAll As Boolean
        Get
            ' All returns True on an empty collection, so with no destination files this reports
            ' True.
            _selectAll = DestinationFileViewModels.All(Function(destinationFile) destinationFile.SelectAll)
            Return _selectAll
        End Get
        Set(value As Boolean)
            ' Setting pushes the value down to every file; each file's own SelectAll notification
            ' is then relayed through OnDestinationFileViewModelPropertyChanged.
            If _selectAll = value Then
                Exit Property
            End If

            _selectAll = value
            For Each destinationFile In DestinationFileViewModels
                destinationFile.SelectAll = _selectAll
            Next

            NotifyPropertyChanged("SelectAll")
        End Set
    End Property

    Public Property IgnoreOutDatedWarnings As Boolean
        Get
            Return _ignoreOutDatedWarnings
        End Get
        Set(value As Boolean)
            If _ignoreOutDatedWarnings <> value Then
                _ignoreOutDatedWarnings = value

                NotifyPropertyChanged("IgnoreOutDatedWarnings")
            End If
        End Set
    End Property

    Public Property IncludeAllOpenDocuments As Boolean
        Get
            Return _includeAllOpenDocuments
        End Get
        Set(value As Boolean)
            If _includeAllOpenDocuments = value Then
                Exit Property
            End If

            ' The background pass iterates DestinationFileViewModels, so it is cancelled before
            ' the collection is rebuilt, and a new pass starts on the new set.
            CancelSetSectionNumbers()
            _includeAllOpenDocuments = value
            FillDestinationFileViewModels()
            StartSettingSectionNumbers()
            NotifyPropertiesChanged("IncludeAllOpenDocuments", "CanBreakAllLinks")
        End Set
    End Property

    Public ReadOnly Property CanBreakAllLinks As Boolean
        Get
            ' Break-all cleans only the active document, so it is offered only when the list is
            ' not widened to other open documents.
            Return GetTotalLinksCount() > 0 AndAlso Not IncludeAllOpenDocuments
        End Get
    End Property

    Public ReadOnly Property AtLeastOneSelectedLink As Boolean
        Get
            Return GetSelectedLinksCount() > 0
        End Get
    End Property

    Public Property SelectionMessage As String
        Get
            Return _selectionMessage
        End Get
        Private Set(value As String)
            If _selectionMessage <> value Then
                _selectionMessage = value
                NotifyPropertyChanged("SelectionMessage")
            End If
        End Set
    End Property

    Public Property Locked As Boolean
        Get
            Return _locked
        End Get
        Private Set(ByVal value As Boolean)
            ' True for the whole of TryToUpdateList, including when it ends with an exception,
            ' because the Finally block clears it.
            If (_locked = value) Then
                Exit Property
            End If

            _locked = value
            NotifyPropertyChanged("Locked")
        End Set
    End Property

    Private ReadOnly Property SelectedLinkViewModels As IEnumerable(Of LinkViewModel)
        Get
            ' Flattens selected links in file order, then link order; positions in this sequence
            ' are matched against update results and drive the loop in TryOpenSource.
            Return DestinationFileViewModels.SelectMany(Function(dest) dest.SelectedLinkViewModels)
        End Get
    End Property

    Public ReadOnly Property DestinationFileViewModels As ObservableCollection(Of DestinationFileViewModel)

    Public Property UpdateCommand As ICommand
    Public Property BreakAllLinksCommand As ICommand
    Public Property OpenSourceCommand As ICommand
    Public Property DisplaySourceInformationCommand As ICommand

    Public ReadOnly Property UpdateOngoing As Boolean
        Get
            Return _updateCancellationTokenSource IsNot Nothing
        End Get
    End Property

    Private _excelLinkManagerToggleIsChecked As Boolean

    Public Property ExcelLinkManagerToggleIsChecked As Boolean
        Set(value As Boolean)
            ' The assigned value is ignored. While unchecked, any set marks the toggle checked and
            ' starts the toggle; once checked, nothing in this class clears the field, so later
            ' sets do nothing.
            If _excelLinkManagerToggleIsChecked Then Return

            _excelLinkManagerToggleIsChecked = True
            NotifyPropertyChanged(NameOf(ExcelLinkManagerToggleIsChecked))
            ToggleExcelLinkManager().FireAndForget()
        End Set
        Get
            Return _excelLinkManagerToggleIsChecked
        End Get
    End Property

    ''' <summary>
    ''' If the setting is already on, it is switched off and the ribbon refreshed, and nothing else
    ''' happens. Otherwise the opt-in is tracked and the setting switched on. After a 500 ms pause,
    ''' the window is asked to close and the Excel link manager is opened.
    ''' </summary>
    Private Async Function ToggleExcelLinkManager() As Task
        If UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll Then
            UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll = False
            LorviLinRibbon.TryInvalidateRibbon()
            Return
        End If

        StatsTracker.TrackSingleAction(LorviLinActions.PPTXLLinkManagerOptInPreview)
        UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll = True
        LorviLinRibbon.TryInvalidateRibbon()
        await Task.Delay(500)

        ShouldBeClosed = True
        _excelLinkManagerService.OpenExcelLinkManager()
    End Function

    Public ReadOnly Property ExcelLinkManagerIsAvailable As Boolean
        Get
            Return _excelLinkManagerService.IsSupported()
        End Get
    End Property

    Sub New(ByVal destAppSelection As IDestAppSelection,
            existingResults As Dictionary(Of LorviLinLinkBase, UpdateResultDetail), presentationHadHiddenTextExports As Boolean,
            excelLinkManagerService As IExcelLinkManagerService,
            modalWindowDisplayer As IModalWindowDisplayer)
        UpdateCommand = New ActionCommand(AddressOf LaunchUpdates, True, "Update All launch updates")
        BreakAllLinksCommand = New ActionCommand(AddressOf BreakAllLinks, True, "Update All break all links")
        OpenSourceCommand = New ActionCommand(AddressOf TryOpenLatestSource, True, "Update All open source")
        DisplaySourceInformationCommand = New ActionCommand(AddressOf DisplaySourceInformation, True, "Update All display source information")
        ' The toggle starts in the stored setting's state; when that setting is on, the setter
        ' above ignores every change.
        _excelLinkManagerToggleIsChecked = UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll

        _applicationWrapper = destAppSelection.ApplicationWrapper
        _DestinationFileViewModels = New ObservableCollection(Of DestinationFileViewModel)
        ' _selectAll is already False, so this setter exits at once, and no files exist yet
        ' anyway.
        SelectAll = False
        TextExportsWereHidden = presentationHadHiddenTextExports
        _excelLinkManagerService = excelLinkManagerService
        _modalWindowDisplayer = modalWindowDisplayer
        ' Only construction passes the current selection and prior results; later refreshes pass
        ' empty ones.
        FillDestinationFileViewModels(destAppSelection.GetSelectedLinks().ToList(), existingResults)
    End Sub

    Private Sub FillDestinationFileViewModels(selectedLinks As List(Of LorviLinLinkBase), existingResults As Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
        Dim linksByFile = GetLinksByFile()
        ' With more groups than items, only missing file names are added; otherwise items whose
        ' file is gone are removed. For example, 2 items and 3 groups adds one item, while 3 items
        ' and 2 groups removes the item not among those 2 names.
        If DestinationFileViewModels.Count < linksByFile.Count Then
            AddDestinationFiles(linksByFile, selectedLinks, existingResults)
        Else
            ' Items are matched on the FileOrFolderName part of the group key, the same value
            ' AddDestinationFiles compares.
            ClearDestinationFileViewModelsExcept(linksByFile.Select(Function(link) link.Key.ToStructuredPath().FileOrFolderName).ToHashSet())
        End If

        ' Shared flag, so it applies to every DestinationFileViewModel instance at once.
        DestinationFileViewModel.OnlyOneFile = DestinationFileViewModels.Count = 1

        SelectionMessage = GetSelectedCountMessage()
        NotifyPropertiesChanged("DestinationFileViewModels", "SelectAll", "CanBreakAllLinks", "AtLeastOneSelectedLink")
    End Sub

    Private Sub FillDestinationFileViewModels()
        ' Refill with no selection and no earlier results; items that already exist keep their own
        ' state.
        FillDestinationFileViewModels(New List(Of LorviLinLinkBase), New Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
    End Sub

    Private Function GetLinksByFile() As List(Of IGrouping(Of String, LorviLinLinkBase))
        ' Scope follows IncludeAllOpenDocuments, and each group key is the link's FileName.
        Dim allExportedData = If(IncludeAllOpenDocuments, _applicationWrapper.GetAllExportedDataFromAllOpenedDocuments(), _applicationWrapper.GetAllExportedDataFromActiveDocument())

        Return allExportedData.GroupBy((Function(link) link.FileName)).ToList()
    End Function

    Private Sub AddDestinationFiles(linksByFile As List(Of IGrouping(Of String, LorviLinLinkBase)), selectedLinks As List(Of LorviLinLinkBase),
                                    existingResults As Dictionary(Of LorviLinLinkBase, UpdateResultDetail))
        Dim existingFileNames = DestinationFileViewModels.Select(Function(file) file.FileName).ToHashSet()

        Dim linksNotInList = linksByFile.Where(Function(file) Not existingFileNames.Contains(file.Key.ToStructuredPath().FileOrFolderName)).ToList()
        For Each fileLinks In linksNotInList
            Dim destinationFileViewModel = New DestinationFileViewModel(fileLinks.Key, fileLinks.ToList(), selectedLinks, existingResults, _modalWindowDisplayer)

            DestinationFileViewModels.Add(destinationFileViewModel)
            ' Subscribed so selection changes in a file refresh the counts message here;
            ' ClearDestinationFileViewModelsExcept detaches the handler again.
            AddHandler destinationFileViewModel.PropertyChanged, AddressOf OnDestinationFileViewModelPropertyChanged
        Next
    End Sub

    Private Sub ClearDestinationFileViewModelsExcept(filesToKeep As HashSet(Of String))
        Dim destinationFilesToRemove = DestinationFileViewModels.Where(Function(file) Not filesToKeep.Contains(file.FileName)).ToList()
        For Each destinationFile In destinationFilesToRemove
            RemoveHandler destinationFile.PropertyChanged, AddressOf OnDestinationFileViewModelPropertyChanged
            DestinationFileViewModels.Remove(destinationFile)
        Next
    End Sub

    Private Sub OnDestinationFileViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Only these two property names are relayed; other changes are ignored.
        If e.PropertyName = "SelectionCount" Then
            SelectionMessage = GetSelectedCountMessage()
            NotifyPropertiesChanged("AtLeastOneSelectedLink")
        ElseIf e.PropertyName = "SelectAll" Then
            NotifyPropertyChanged("SelectAll")
        End If
    End Sub

    Private Function GetSelectedCountMessage() As String
        Dim linksSelectedCount As Integer = GetSelectedLinksCount()

        Dim totalLinksCount As Integer = GetTotalLinksCount()

        ' The format receives the selected count first and the total second.
        Return String.Format(Messages.UpdateAllWindow.SelectedItems, linksSelectedCount, totalLinksCount)
    End Function

    Private Function GetTotalLinksCount() As Integer
        Return DestinationFileViewModels.Sum((Function(dest) dest.LinkViewModels.Count))
    End Function

    Private Function GetSelectedLinksCount() As Integer
        Return DestinationFileViewModels.Sum((Function(dest) dest.SelectionCount))
    End Function

    Private Sub BreakAllLinks()
        Log.Error("User asked to delete all lorvilin links")

        Dim userPromptService = NinjectHelpers.NinjectKernel.Get(Of UserPrompts.IUserPromptService)()
        ' Nothing is removed unless the user confirms the warning.
        Dim reply = userPromptService.Warn(New UserWarningParameters(Messages.Instance.Common.TitleWarning, Messages.Instance.ExcelWordPptLink.RemoveAllLorviLinLinks.WarningMessage))
        If reply <> Message.UserChoices.Confirmation Then Return

        ' Always the active document, whatever IncludeAllOpenDocuments says, which matches
        ' CanBreakAllLinks being false in the wider scope.
        Dim allLinks = _applicationWrapper.GetAllExportedDataFromActiveDocument()

        LinkCleaner.CleanActiveDocument(allLinks)
        ' Rebuilds the list so the removed links disappear from it.
        FillDestinationFileViewModels()
    End Sub

    Private Sub TryOpenLatestSource()
        Try
            ' With Excel running, a state-only pass first refreshes UpdateResultMessage, which
            ' OpenSourceInExcel reads; a second pass afterwards shows the state after opening.
            If UpdateAllManager.IsExcelOpen() Then
                TryToUpdateList(True)
            End If
            ' openExcelFirst is true when Excel is not running, which sends only the first link
            ' through the path that starts Excel.
            TryOpenSource(Not UpdateAllManager.IsExcelOpen())
            TryToUpdateList(True)
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Update Excel imports sources")
        End Try
    End Sub

    Private Sub TryOpenSource(openExcelFirst As Boolean)
        Dim progressBar As WaitForm = OpenWaitBar()

        ' Counted once; each iteration then re-enumerates the selection to reach item i.
        Dim updatedCount As Integer = SelectedLinkViewModels.Count()
        Try
            For i = 0 To updatedCount - 1
                ' Percentage of links handled so far; with 4 selected links the bar moves to 25,
                ' 50, 75 and 100.
                progressBar.SetProgress(((i + 1) * 100 / updatedCount))
                Dim currentItem As LinkViewModel = SelectedLinkViewModels.ElementAtOrDefault(i)
                OpenSourceInExcel(i, currentItem, openExcelFirst)
            Next
        Finally
            ' The bar is terminated even when opening a source throws.
            progressBar.Terminate()
        End Try
    End Sub

    Private Shared Function OpenWaitBar() As WaitForm
        Dim progressBar As WaitForm = WaitForm.GetInstance(True)

        progressBar.SetTitle(Messages.Instance.ExcelWordPptLink.UpDateAllForm.OpeningSourceFiles)
        progressBar.ShowM(500)
        Return progressBar
    End Function

    Private Sub OpenSourceInExcel(i As Integer, currentItem As LinkViewModel, openExcelFirst As Boolean)
        Dim link = currentItem.Link

        If (Not i = 0 OrElse Not openExcelFirst) Then
            ' A successful pass writes "workbook\sheet" into UpdateResultMessage, so a backslash
            ' there is passed on as linkHasNotBeenRenamed.
            Dim linkHasNotBeenRenamed As Boolean = currentItem.UpdateResultMessage.Contains("\")
            UpdateAllManager.TryToOpenSourceFileWithExcelOpen(link, linkHasNotBeenRenamed)
            Return
        End If

        UpdateAllManager.TryToStartExcelAndOpenSource(link)
    End Sub

    Private Sub LaunchUpdates()
        Try
            TrackOptions()
            ' The token source exists only for this call; UpdateOngoing stays true until the
            ' Finally block clears it.
            _updateCancellationTokenSource = New CancellationTokenSource()
            TryToUpdateList(False, _updateCancellationTokenSource.Token)
        Finally
            _updateCancellationTokenSource?.Dispose()
            _updateCancellationTokenSource = Nothing
        End Try
    End Sub

    Private Sub TrackOptions()
        If _includeAllOpenDocuments Then
            StatsTracker.TrackSingleAction(LorviLinActions.UpdateAllWithIncludeOpenDocuments)
        End If
        If _ignoreOutDatedWarnings Then
            StatsTracker.TrackSingleAction(LorviLinActions.UpdateAllWithIgnoreOutdatedData)
        End If
    End Sub

    Private Sub DisplaySourceInformation()
        ' Same steps as an update, but with onlyUpdateState true.
        TryToUpdateList(True)
    End Sub

    ' Update list of Excel Import
    Private Sub TryToUpdateList(onlyUpdateState As Boolean, Optional cancelToken As CancellationToken = Nothing)
        ' Runs the selection check, resets each file's sources, runs the update, then displays
        ' successful results. A cancelled token stops the sequence after any of the first three
        ' steps; the default token is never cancelled.
        Log.Info("Start updating selected links list")
        Locked = True
        Mouse.OverrideCursor = Cursors.Wait


        Try
            ' Only shows a message when nothing is selected; the sequence continues, and Update
            ' does nothing because there are no selected links.
            CheckLinkSelection()
            If cancelToken.IsCancellationRequested Then
                Return
            End If

            ArrangeDestinationsList()

            If cancelToken.IsCancellationRequested Then
                Return
            End If

            Update(onlyUpdateState, cancelToken)

            If cancelToken.IsCancellationRequested Then
                Return
            End If

            DisplaySheetUsedAndUpdateLinkObjectForSuccessfulUpdates(onlyUpdateState)

            Log.Info("Successfully updated selected links list")
        Catch ex As Exception
            ' Any exception, including Update's missing-Excel error, goes to the shared handler,
            ' and the Finally block still unlocks the view.
            UpdateAllManager.HandleUpdateLinksException(ex)
        Finally
            Locked = False
            Mouse.OverrideCursor = Nothing

            ' Collect, run finalizers, then collect again, so objects freed by finalizers, such as
            ' Office interop wrappers, are also reclaimed.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Try

        Log.Info("Done updating selected links list")
    End Sub

    Private Sub Update(onlyUpdateState As Boolean, cancellationToken As CancellationToken)
        Dim selectedLinks As List(Of LorviLinLinkBase) = DestinationFileViewModels.SelectMany(Function(dest) dest.SelectedLinks).ToList()
        _updateResult = New ObservableCollection(Of UpdateResultDetail)
        ' The handler captures onlyUpdateState, so each result added during this call is displayed
        ' in the matching mode.
        AddHandler _updateResult.CollectionChanged, Sub(sender, e) UpdateDisplayAfterItemUpdate(onlyUpdateState, e)

        If selectedLinks.Count <> 0 Then
            Dim excelObjects = ExcelAppFinder.GetExcelObjects()

            If cancellationToken.IsCancellationRequested Then
                Return
            End If

            ' With selected links but no Excel objects found, the error is thrown and shown
            ' through HandleUpdateLinksException.
            If excelObjects.Count = 0 Then
                Throw New ErrorMessageException(Messages.Instance.Excel.ExcelMissing)
            End If

            LorviLinLinkBase.UpdateHideCommentsAndDeactivate(excelObjects, selectedLinks, _updateResult, onlyUpdateState, IgnoreOutDatedWarnings,
                                                            cancellationToken)
        End If
    End Sub

    Private Sub ArrangeDestinationsList()
        'set first available clickable value
        For Each item In DestinationFileViewModels
            item.ResetAvailableSources()
            item.SetSelectedFirst()
        Next
        ' The counter starts at 0 out of the total; UpdateSelectionMessage then raises the first
        ' number by one per result.
        SelectionMessage = Messages.Instance.ExcelWordPptLink.UpDateAllForm.UpdatedCount.Replace("YY", GetTotalLinksCount().ToString()).Replace("XX", "0")
    End Sub

    Private Sub CheckLinkSelection()
        If GetSelectedLinksCount = 0 Then
            UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.NoFieldOrShapeSelected, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical,
                                  Messages.Instance.Common.TitleActionImpossible)
            Return
        End If
    End Sub

    Private Sub UpdateDisplayAfterItemUpdate(onlyUpdateState As Boolean, e As Specialized.NotifyCollectionChangedEventArgs)
        Try
            Select Case e.Action
                Case Specialized.NotifyCollectionChangedAction.Add
                    ' Results arrive in selection order, so the new item's index picks its
                    ' LinkViewModel in SelectedLinkViewModels.
                    Dim linkViewModel As LinkViewModel = Me.SelectedLinkViewModels.ElementAtOrDefault(e.NewStartingIndex)
                    Log.Info("Update list of Excel Import : finished updated " & linkViewModel.Name)
                    linkViewModel.DisplayResults(DirectCast(e.NewItems(0), UpdateResultDetail), onlyUpdateState)
                    ' Single throws unless exactly one file holds the link; that exception, like
                    ' any other here, is only logged.
                    RaiseEvent LinkUpdated(linkViewModel.Index, DestinationFileViewModels.Single(Function(d) d.LinkViewModels.Contains(linkViewModel)))
                    UpdateSelectionMessage()
                    Engine.Instance.DoEvents(True)
            End Select
        Catch ex As Exception
            Log.Error($"error in {NameOf(UpdateDisplayAfterItemUpdate)}", ex)
        End Try
    End Sub

    Private Sub UpdateSelectionMessage()
        ' Matches digits that follow a space and precede a slash, so "Updated 3/10" becomes
        ' "Updated 4/10"; a message without that pattern stays unchanged.
        Dim selectedCountRegex As Regex = New Regex("(?<= )\d+(?=/)")
        SelectionMessage = selectedCountRegex.Replace(SelectionMessage, Function(m) CStr(CInt(m.Value) + 1))
    End Sub

    Private Sub DisplaySheetUsedAndUpdateLinkObjectForSuccessfulUpdates(onlyUpdateState As Boolean)
        ' Result i belongs to the i-th selected LinkViewModel, because both share positions.
        For i = 0 To _updateResult.Count - 1
            Dim result As UpdateResultDetail = _updateResult(i)
            If result.Result = UpdateResult.Ok Then
                Dim link As LinkViewModel = SelectedLinkViewModels.ElementAtOrDefault(i)
                ' This "workbook\sheet" text is what OpenSourceInExcel later tests for a
                ' backslash.
                link.UpdateResultMessage = result.SourceWbName & "\" & result.SourceSheetName
                If Not onlyUpdateState Then link.UpdateResultMessage = String.Concat(Messages.Instance.ExcelWordPptLink.UpdateResults.Updated, ": ",
                                                                                     link.UpdateResultMessage)
                ' Only successful links get a new link object built from their exported data.
                RecreateLink(link)
            End If
        Next
    End Sub

    Private Shared Sub RecreateLink(linkViewModel As LinkViewModel)
        Dim lorviLinLinkBase As LorviLinLinkBase = linkViewModel.Link
        Dim exportedData As IExportedData = lorviLinLinkBase.ExportedData
        Dim lorviLinLink As ILorviLinLink = exportedData.ToLorviLinLink()
        ' DirectCast throws if the rebuilt link is not a LorviLinLinkBase.
        linkViewModel.Link = DirectCast(lorviLinLink, LorviLinLinkBase)
    End Sub

    Public Sub CancelUpdate()
        Try
            ' No-op when no update is running.
            If _updateCancellationTokenSource Is Nothing Then Return
            Log.Info("Canceling Update per user request")

            _updateCancellationTokenSource?.Cancel()
        Catch ex As Exception
            Log.Error($"unexpected exception in {NameOf(CancelUpdate)}", ex)
        End Try
    End Sub

    Dim _shouldBeClosed As Boolean

    Public Sub StartSettingSectionNumbers()
        ' Each call creates a new source, and only the latest one is reachable by
        ' CancelSetSectionNumbers.
        _sectionNumbersCancellationTokenSource = New CancellationTokenSource()
        Dim token As CancellationToken = _sectionNumbersCancellationTokenSource.Token

        ' Runs on the thread pool without the caller waiting; any exception is logged rather than
        ' propagated.
        Task.Run(
        Async Function()
            Try
                Await SetSectionNumbersAsync(token)
            Catch ex As Exception
                Log.Error($"Unexpected exception in {NameOf(StartSettingSectionNumbers)}", ex)
            End Try
        End Function)
    End Sub

    Private Async Function SetSectionNumbersAsync(cancellationToken As CancellationToken) As Task
        For Each destinationFileViewModel In DestinationFileViewModels
            For Each link In destinationFileViewModel.LinkViewModels
                Await link.TrySetSectionNumberAsync()
                ' Checked after each link, so a cancel takes effect only once the current link's
                ' section number is done.
                If cancellationToken.IsCancellationRequested Then Return
            Next
        Next
    End Function

    Public Sub CancelSetSectionNumbers()
        Try
            Log.Info("Canceling Section Numbers calculation")
            ' If no pass was ever started, the field is Nothing, and the resulting exception is
            ' logged like any other.
            _sectionNumbersCancellationTokenSource.Cancel()
        Catch ex As Exception
            Log.Error($"unexpected exception in {NameOf(CancelSetSectionNumbers)}", ex)
        End Try
    End Sub

End Class
End Namespace
