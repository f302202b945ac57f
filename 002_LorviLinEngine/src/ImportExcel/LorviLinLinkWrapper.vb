' Wraps one stored link from a Word or PowerPoint document to an Excel source and carries out the
' user actions on it. FillPotentialSources asks WorkbookParser for candidate sources that match
' the stored source information, filters out duplicates, and stores the result in
' PotentialSources; CleanObjects later disposes that same list. Update refreshes the link's data
' from a chosen source, ForceLink rebinds the stored identifier to a source, and OpenWorkbook
' opens the recorded source file.
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools

Namespace ImportExcel
Friend Class LorviLinLinkWrapper

	Private ReadOnly _link As ILorviLinLink

	Friend ReadOnly Property PotentialSources As List(Of IImportSource)

	Friend ReadOnly Property SourceWorkbookFriendlyName As String
		Get
			Return _link.StoredSourceInformation.SourceWbFriendlyName
		End Get
	End Property

	Friend Sub New(link As ILorviLinLink)
		_link = link
	End Sub

	Friend Function GetLastExportDate() As DateTime
		Return ExportID.GetTimeFromString(_link.StoredSourceInformation.Id.StrLastExportDate)
	End Function

	Friend Sub FillPotentialSources()
		Dim sources = WorkbookParser.GetPotentialSources(_link.StoredSourceInformation)
		' The list is handed to the duplicate handling before it is stored, so PotentialSources
		' receives the list after that handling.
		DeleteDuplicatesIfAny(sources)
		_PotentialSources = sources
	End Sub

	Private Sub DeleteDuplicatesIfAny(sources As List(Of IImportSource))
		Dim conflictingState = New ConflictStateFinder(sources, _link).ComputeState()
		LorviLinLinkBase.UnrecordDuplicatesAndUpdateSources(conflictingState, sources)
	End Sub

	Friend Sub OpenWorkbook(Optional successCallBack As Action = Nothing)
		Try
			Dim opener = New SourceFileOpener(True, Function() True, True, False)
			Dim result = opener.Open(_link)
			' A fresh open and an already-open workbook both count as success, and either one runs
			' the callback when one is given.
			If result = OpenSourceFileResult.Success OrElse result = OpenSourceFileResult.AlreadyOpened Then
				If successCallBack Is Nothing Then
					Return
				Else
					successCallBack()
				End If
			Else
				' A forwarded open is not a failure, so no message is shown and the opener is not
				' closed.
				If result = OpenSourceFileResult.OpenActionForwardedToIManage Then Return
				SourceFinder.ImpossibleActionMessageOnOpenFail(result)
				opener.Close()
			End If
		Catch ex As Exception
			' Any exception is sent to the engine's handler instead of reaching the caller.
			Engine.Instance.HandleException(ex, "Open Excel import source", True, Nothing)
		End Try
	End Sub

	Friend Function Update(importSource As IImportSource) As Boolean
		SourceFileOpener.CheckIfExcelAvailable(importSource.Wb.Application, False)
		Dim excelApps = ExcelAppFinder.GetExcelObjects()
		' With no Excel instance found, the update is refused with a critical message before
		' anything is changed.
		If excelApps.Count = 0 Then
			UserDialog.ShowMsgBox(Messages.Instance.Excel.ExcelMissing, MsgBoxStyle.Critical + vbQuestion + vbMsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
			Return False
		End If
		' The Using block disposes the deactivator on every return path, including the early
		' failures below.
		Using excelDeactivator = New ExcelDeactivator(excelApps)
			excelDeactivator.Execute()

			' The checks run in this order: source deleted by the user, source availability, then
			' destination readiness. The first check that fails ends the update with False.
			If importSource.DeletedByUser Then
				UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.UpdateWbList, MsgBoxStyle.Critical + vbQuestion + vbMsgBoxSetForeground, Messages.Instance.ExcelWordPptLink.UpdateFailed)
				Return False
			End If
			Dim availability = importSource.GetAvailability(True)
			If Not availability.IsOk Then
				UserDialog.ShowMsgBox(availability.UserFriendlyText, MsgBoxStyle.Critical + vbQuestion + vbMsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
				Return False
			End If
			If Not _link.IsDestAppReady(True) Then Return False
			_link.UpdateDataFromObject(importSource)
			Return True
		End Using
	End Function

	Friend Function UpdateAndShowSuccessMessage(importSource As IImportSource) As Boolean
		Dim result = Update(importSource)
		If Not result Then Return False
		' Any destination other than Word is treated as PowerPoint when choosing the success
		' message.
		If _link.DestinationApplication = ExportDestination.Word Then
			OfficeObjectsWrappers.WordSelectionWrapper.ShowSuccessMessage()
		Else
			OfficeObjectsWrappers.PptSelectionWrapper.ShowSuccessMessage()
		End If
		Return True
	End Function

	Friend Sub ForceLink(source As IImportSource)
		SourceFileOpener.CheckIfExcelAvailable(source.Wb.Application, False)
		Dim storedInformation = _link.StoredSourceInformation
		' The exported data is cast to the type that matches the link class: shape links and
		' PowerPoint text links get their own types, and every other link is treated as a Word
		' field.
		If TypeOf _link Is LorviLinLinkBaseShape Then
			storedInformation.Id.ForceLink(DirectCast(_link.ExportedData, ExportedData.IExportedShape), source, storedInformation.PictureAppearance)
		ElseIf TypeOf _link Is LorviLinLinkPowerPointText Then
			storedInformation.Id.ForceLink(DirectCast(_link.ExportedData, OfficeObjectsWrappers.PptHyperlinkWrapper), source, storedInformation.PictureAppearance)
		Else
			storedInformation.Id.ForceLink(DirectCast(_link.ExportedData, ExportedData.ExportedWordField), source, storedInformation.PictureAppearance)
		End If
	End Sub

	Friend Sub CleanObjects()
		Try
			' Each source is disposed before the list is dropped. Two collections around
			' WaitForPendingFinalizers let pending finalizers run before the second pass reclaims
			' what they released; any error in this cleanup is swallowed.
			For Each source As IImportSource In _potentialSources
				source.Dispose()
			Next
			_potentialSources.Clear()
			_potentialSources = Nothing
			GC.Collect()
			GC.WaitForPendingFinalizers()
			GC.Collect()
		Catch
		End Try
	End Sub
End Class
End Namespace
