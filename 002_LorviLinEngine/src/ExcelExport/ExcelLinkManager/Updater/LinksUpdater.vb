' Runs bulk updates and source resolution for Excel-backed links inside a wait window, working
' against whichever Excel instances are currently running. Update copies each link, feeds the
' copies to LorviLinLinkBase.UpdateHideCommentsAndDeactivate, and shows progress as results
' arrive. Resolve updates each link against the import source it is paired with and passes the
' successful results to the link repository. Both paths check first that Excel is running, and
' both send failures to HandleUpdateLinksException.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace ExcelExport.ExcelLinkManager.Updater
Public Class LinksUpdater
	Implements ILinksUpdater

	''' <summary>
	''' Receives the LinkUpdate batches that Resolve produces, including the NoSourcesIssue batch
	''' written when Excel is missing.
	''' </summary>
	Private ReadOnly _linkRepository As ILinkRepository
	''' <summary>
	''' Handed to every wait window created by ExecuteWithWaitWindow.
	''' </summary>
	Private ReadOnly _threadDispatcher As IThreadDispatcher
	Private ReadOnly _powerpointEngine As IPowerpointEngine

	Public Sub New(linkRepository As ILinkRepository, threadDispatcher As IThreadDispatcher, powerpointEngine As IPowerpointEngine)
		_linkRepository = linkRepository
		_threadDispatcher = threadDispatcher
		_powerpointEngine = powerpointEngine
	End Sub

	Private Const UnexpectedFailure As Integer = &H8000FFFF
	Private Const UnknownLegacyHresult As Integer = -214718860

	''' <summary>
	''' The two COM error codes below get a "too many imports" message box. Any other exception goes
	''' to the engine's general handler. Both branches log a fatal entry afterwards.
	''' </summary>
	Private Shared Sub HandleUpdateLinksException(ex As Exception)
		Dim comException = TryCast(ex, COMException)
		If comException IsNot Nothing AndAlso (comException.ErrorCode = UnexpectedFailure OrElse comException.ErrorCode = UnknownLegacyHresult) Then
			'we suppose there are too many links
			UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.BulkUpdateFailureTooManyImport, MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
		Else
			Engine.Instance.HandleException(ex, "ELM Excel imports", True, Nothing)
		End If
		Logging.Log.Fatal("Update of Excel import list has failed", ex)
	End Sub

	Public Function Update(links As IList(Of LorviLinLinkBase), ignoreOutdatedDataWarnings As Boolean) As List(Of UpdateResultDetail) Implements ILinksUpdater.Update
		' An empty input returns at once, before any Excel lookup or window.
		If Not links.Any Then Return New List(Of UpdateResultDetail)

		Dim updateResultDetail As List(Of UpdateResultDetail) = New List(Of UpdateResultDetail)
		Dim excelApps As List(Of Microsoft.Office.Interop.Excel.Application)
		Try
			' If the lookup throws, the error is reported and an empty result is returned, so
			' callers never see the exception.
			excelApps = ExcelAppFinder.GetExcelObjects()
		Catch ex As Exception
			HandleUpdateLinksException(ex)
			Return New List(Of UpdateResultDetail)
		End Try

		If Not excelApps.Any Then
			_powerpointEngine.HandleException(New ErrorMessageException(Messages.Instance.Excel.ExcelMissing), "Excel Link Manager Update", True, Nothing)
			Return New List(Of UpdateResultDetail)
		End If

		ExecuteWithWaitWindow(
			Async Function(status, dispatcher)
				' Each link is replaced by a copy rebuilt from its exported data. OfType drops
				' copies that are not LorviLinLinkBase, and onlyUpdateState is always False from
				' here.
				updateResultDetail =
					Await Update(excelApps, links.Select(Function(link) GetLinkToUpdate(link)).OfType(Of LorviLinLinkBase).ToList(),
						False, ignoreOutdatedDataWarnings, status, dispatcher)
				Dim slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange
				' This restores the slide selection that was active before the update. If reading
				' the range throws, the selection is only cleared.
				Try
					slideRange = _powerpointEngine.Application.ActiveWindow.Selection.SaferSlideRange()
					_powerpointEngine.Application.ActiveWindow.Selection.Unselect()
					slideRange.Select()
				Catch ex As Exception
					_powerpointEngine.Application.ActiveWindow.Selection.Unselect()
				End Try
				status.Details = ExcelCommonMessages.ExcelLinkManager.AlmostDone
			End Function)

		Return updateResultDetail
	End Function

	''' <summary>
	''' The work runs synchronously, and an already-completed task wraps the collected results.
	''' Results are gathered in an observable collection so each addition can drive the progress
	''' text.
	''' </summary>
	Private Shared Function Update(excelInstances As List(Of Microsoft.Office.Interop.Excel.Application), links As List(Of LorviLinLinkBase), onlyUpdateState As Boolean, ignoreDateConflicts As Boolean, status As IStatusDisplay, dispatcher As IThreadDispatcher) As Task(Of List(Of UpdateResultDetail))

		Dim results As ObservableCollection(Of UpdateResultDetail) = New ObservableCollection(Of UpdateResultDetail)
		AddHandler results.CollectionChanged, Sub(sender, e) UpdateWaitWindowDetails(e, links.Count, status)

		Dim cancellationTokenSource = New CancellationTokenSource()
		Dim cancellation = cancellationTokenSource.Token
		' The window's stop action cancels the token that the bulk update receives, so stopping is
		' cooperative.
		status.OfferAlternateAction(AddressOf cancellationTokenSource.Cancel, ExcelCommonMessages.ExcelLinkManager.StopUpdating, String.Empty, True)

		LorviLinLinkBase.UpdateHideCommentsAndDeactivate(excelInstances, links, results, onlyUpdateState, ignoreDateConflicts, cancellation)

		Return Task.FromResult(results.ToList())


	End Function

	''' <summary>
	''' Wraps the callback in a wait window bound to the shared thread dispatcher. Errors escaping
	''' the callback go to the default error window.
	''' </summary>
	Private Sub ExecuteWithWaitWindow(asyncAction As Func(Of IStatusDisplay, IThreadDispatcher, Task))
		Dim asyncWaitWindowViewModel = New AsyncWaitWindowViewModel(ExcelCommonMessages.ExcelLinkManager.StartUpdatingLinks, String.Empty)
		Dim asyncWaitWindowAction = New AsyncWaitWindowAction(AddressOf asyncAction.Invoke, asyncWaitWindowViewModel, _threadDispatcher)
		Dim asyncWaitWindow = New AsyncWaitWindow(asyncWaitWindowViewModel, asyncWaitWindowAction, Engine.Instance)
		asyncWaitWindow.ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
	End Sub

	Private Shared Sub UpdateWaitWindowDetails(e As NotifyCollectionChangedEventArgs, totalNbLinks As Integer, status As IStatusDisplay)
		Select Case e.Action
			Case NotifyCollectionChangedAction.Add
				' Only additions update the text. For example, a result added at index 2 of 10
				' links passes 3 and 10 to the format.
				status.Details = String.Format(ExcelCommonMessages.ExcelLinkManager.UpdatingLinks, e.NewStartingIndex + 1, totalNbLinks)
			Case Else
		End Select
	End Sub

	''' <summary>
	''' Works on a copy of the link. When permanentlyAssignSource is set, the source is forced onto
	''' the wrapper before updating. A failed update yields Nothing; a success pairs the original
	''' link with a new link rebuilt from the copy's exported data.
	''' </summary>
	Private Shared Function GetSuccessfulUpdateOrNothing(link As LinkWithAssociatedSlide, importSource As IImportSource, permanentlyAssignSource As Boolean) As LinkUpdate
		Dim linkToUpdate = GetLinkToUpdate(link.LorviLinLink)
		Dim linkWrapper = New LorviLinLinkWrapper(linkToUpdate)
		If permanentlyAssignSource Then linkWrapper.ForceLink(importSource)
		Dim linkUpdateResult = linkWrapper.Update(importSource)
		If Not linkUpdateResult Then Return Nothing

		Dim updatedLink = linkToUpdate.ExportedData.ToLorviLinLink()
		Return New LinkUpdate(link,
			New LinkWithAssociatedSlide(updatedLink, link.NativeSlide, Nothing) With
			{
				.Status = LinkWithAssociatedSlide.UpdateStatus.SuccessfullyUpdated
			})
	End Function

	Private Shared Function GetLinkToUpdate(link As ILorviLinLink) As ILorviLinLink
		Return link.ExportedData.ToLorviLinLink()
	End Function

	Public Async Function Resolve(linksToResolve As IList(Of (LinkWithAssociatedSlide, IImportSource)), permanentlyAssignSource As Boolean) As Task(Of ResolveResult) Implements ILinksUpdater.Resolve

		Try

			' With no Excel running, every link is stored with NoSourcesIssue status and no update
			' is attempted.
			If Not ExcelAppFinder.GetExcelObjects().Any Then

				Await _linkRepository.ProcessAsync(linksToResolve.Select(Function(linkWithSource) New LinkUpdate(linkWithSource.Item1,
				New LinkWithAssociatedSlide(linkWithSource.Item1.LorviLinLink, linkWithSource.Item1.NativeSlide, Nothing) With {.Status = LinkWithAssociatedSlide.UpdateStatus.NoSourcesIssue})).
				ToList())

				Return ResolveResult.ExcelMissing
			End If

			' A single source deleted by the user aborts the whole batch before anything is
			' updated or saved.
			If linksToResolve.Any(Function(linkWithSource) linkWithSource.Item2.DeletedByUser) Then Return ResolveResult.OneOrMoreSourcesDeleted

			Dim successfulUpdates = New List(Of LinkUpdate)
			ExecuteWithWaitWindow(
				Async Function(status, dispatcher)
					Dim updatedLinks =
						linksToResolve.Select(Function(linkWithSource) GetSuccessfulUpdateOrNothing(linkWithSource.Item1, linkWithSource.Item2,
							permanentlyAssignSource)).
							Where(Function(linkUpdate) linkUpdate IsNot Nothing).
							ToList

					successfulUpdates = updatedLinks

					Await _linkRepository.ProcessAsync(successfulUpdates)
				End Function)

			' successfulUpdates starts empty and holds only what the callback stored. An empty
			' input therefore gives 0 = 0, which is AllLinksUpdated.
			Return If(successfulUpdates.Count = linksToResolve.Count, ResolveResult.AllLinksUpdated,
				ResolveResult.OneOrMoreLinksNotUpdated)
		Catch ex As Exception
			HandleUpdateLinksException(ex)
			Return ResolveResult.OneOrMoreLinksNotUpdated
		End Try
	End Function

End Class

End Namespace
